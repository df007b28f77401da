using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	/// <summary>The status bar of the main window; Panels.View shows what the view reports.</summary>
	public class ExplorerStatusBar : StatusStrip
	{
		public class PanelSet
		{
			internal PanelSet()
			{
				View = new ToolStripStatusLabel();
				View.Spring = true;
				View.TextAlign = ContentAlignment.MiddleLeft;
				User = new ToolStripStatusLabel();
			}

			public ToolStripStatusLabel View { get; private set; }
			public ToolStripStatusLabel User { get; private set; }
		}

		public ExplorerStatusBar()
		{
			Panels = new PanelSet();
			Items.Add(Panels.View);
			Items.Add(Panels.User);
		}

		public PanelSet Panels { get; private set; }
	}

	/// <summary>
	/// The navigation tree: the root object and, below each node, the children its object type's
	/// treenode provider gives (read when the node is first expanded). The selected node's object
	/// is the navigation's selection.
	/// </summary>
	public class NavigationControl : UserControl
	{
		private const string Dummy = "\u0001";
		private readonly TreeView m_tree = new TreeView();
		private readonly ExplorerSelectionContainer m_selectionSet = new ExplorerSelectionContainer();
		private readonly ListView m_shortcuts = new ListView();
		private IExplorerObject m_root;

		public NavigationControl()
		{
			m_tree.Dock = DockStyle.Fill;
			m_tree.HideSelection = false;
			m_tree.ImageList = ExplorerApp.ImageManager.GetImageList("stock16x16");
			m_tree.BeforeExpand += OnBeforeExpand;
			m_tree.AfterSelect += OnAfterSelect;
			m_tree.NodeMouseClick += delegate(object sender, TreeNodeMouseClickEventArgs e)
			{
				if (e.Button == MouseButtons.Right)
				{
					m_tree.SelectedNode = e.Node;
					DriverSupport.ShowCommandMenu(m_tree, e.Location, m_selectionSet);
				}
			};
			Controls.Add(m_tree);

			// The user's shortcuts below the tree, each with its object type's image: a click
			// shows the object's view.
			m_shortcuts.Dock = DockStyle.Bottom;
			m_shortcuts.Height = 120;
			m_shortcuts.View = View.Details;
			m_shortcuts.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			m_shortcuts.MultiSelect = false;
			m_shortcuts.SmallImageList = m_tree.ImageList;
			ColumnHeader caption = m_shortcuts.Columns.Add("Shortcuts");
			m_shortcuts.Resize += delegate { caption.Width = m_shortcuts.ClientSize.Width; };
			m_shortcuts.MouseClick += OnShortcutClick;
			Controls.Add(m_shortcuts);
			ExplorerApp.ShortcutMgr.ShortcutsChanged += OnShortcutsChanged;
			OnShortcutsChanged(this, EventArgs.Empty);
		}

		public TreeView Tree
		{
			get { return m_tree; }
		}

		public ListView Shortcuts
		{
			get { return m_shortcuts; }
		}

		private void OnShortcutsChanged(object sender, EventArgs e)
		{
			m_shortcuts.Items.Clear();
			foreach (Connectivity.Explorer.Framework.ShortcutMgr.Shortcut shortcut in ExplorerApp.ShortcutMgr.Shortcuts)
				m_shortcuts.Items.Add(new ListViewItem(shortcut.Name, shortcut.ImageIndex) { Tag = shortcut });
		}

		private void OnShortcutClick(object sender, MouseEventArgs e)
		{
			ListViewItem item = m_shortcuts.GetItemAt(e.X, e.Y);
			ExplorerForm form = FindForm() as ExplorerForm;
			if (e.Button != MouseButtons.Left || item == null || form == null)
				return;
			try
			{
				IExplorerObject obj = ((Connectivity.Explorer.Framework.ShortcutMgr.Shortcut)item.Tag).Resolve();
				if (obj != null)
					form.ShowObjectView(obj);
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show(ex);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				ExplorerApp.ShortcutMgr.ShortcutsChanged -= OnShortcutsChanged;
			base.Dispose(disposing);
		}

		public ExplorerSelectionSet SelectionSet
		{
			get { return m_selectionSet; }
		}

		/// <summary>Shows root (expanded) and selects it.</summary>
		public void SetRoot(IExplorerObject root)
		{
			m_root = root;
			m_tree.Nodes.Clear();
			if (root == null)
				return;
			TreeNode node = MakeNode(root);
			m_tree.Nodes.Add(node);
			node.Expand();
			m_tree.SelectedNode = node;
		}

		/// <summary>
		/// Re-reads the tree, keeping the expanded and selected nodes (by name). WinForms also calls
		/// Refresh to repaint (when the window is disabled behind a dialog and enabled again): while
		/// disabled or already re-reading it only repaints.
		/// </summary>
		public override void Refresh()
		{
			if (m_root == null || m_refreshing || !Enabled)
			{
				base.Refresh();
				return;
			}
			m_refreshing = true;
			try
			{
				RefreshTree();
			}
			finally
			{
				m_refreshing = false;
			}
			base.Refresh();
		}

		private bool m_refreshing;

		private void RefreshTree()
		{
			string selected = m_tree.SelectedNode == null ? null : m_tree.SelectedNode.FullPath;
			ArrayList expanded = new ArrayList();
			CollectExpanded(m_tree.Nodes, expanded);
			m_tree.BeginUpdate();
			m_tree.Nodes.Clear();
			TreeNode root = MakeNode(m_root);
			m_tree.Nodes.Add(root);
			Restore(m_tree.Nodes, expanded);
			m_tree.EndUpdate();
			TreeNode found = selected == null ? null : Find(m_tree.Nodes, selected);
			m_tree.SelectedNode = found ?? root;
		}

		/// <summary>Selects the node of obj among the shown nodes; false when it isn't shown.</summary>
		public bool Select(IExplorerObject obj)
		{
			TreeNode node = FindObject(m_tree.Nodes, obj);
			if (node == null)
				return false;
			m_tree.SelectedNode = node;
			return true;
		}

		private static TreeNode FindObject(TreeNodeCollection nodes, IExplorerObject obj)
		{
			foreach (TreeNode node in nodes)
			{
				if (node.Tag == obj || (node.Tag != null && node.Tag.Equals(obj)))
					return node;
				TreeNode found = FindObject(node.Nodes, obj);
				if (found != null)
					return found;
			}
			return null;
		}

		private TreeNode MakeNode(IExplorerObject obj)
		{
			IExplorerTreenode treenode = obj as IExplorerTreenode;
			TreeNode node = new TreeNode(treenode != null ? treenode.DisplayName : obj.Name);
			node.Tag = obj;
			int image = obj.GetImageIndex(ImageType.Small);
			node.ImageIndex = image < 0 ? 0 : image;
			int open = obj.GetImageIndex(ImageType.Open);
			node.SelectedImageIndex = open < 0 ? node.ImageIndex : open;
			node.Nodes.Add(Dummy);
			return node;
		}

		private void Fill(TreeNode node)
		{
			if (node.Nodes.Count != 1 || node.Nodes[0].Text != Dummy)
				return;
			node.Nodes.Clear();
			IExplorerObject obj = (IExplorerObject)node.Tag;
			IExplorerObjectType type = ExplorerApp.Application.ExplorerTypeManager[obj.GetType()];
			if (type == null || type.TreenodeProvider == null)
				return;
			IList children = type.TreenodeProvider.GetChildren(obj);
			if (children == null)
				return;
			foreach (IExplorerObject child in children)
				node.Nodes.Add(MakeNode(child));
		}

		private void OnBeforeExpand(object sender, TreeViewCancelEventArgs e)
		{
			Cursor old = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				Fill(e.Node);
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show(ex);
			}
			finally
			{
				Cursor.Current = old;
			}
		}

		private void OnAfterSelect(object sender, TreeViewEventArgs e)
		{
			object current = m_selectionSet.GetSingleSelection();
			if (e.Node != null && current != null && current.Equals(e.Node.Tag))
			{
				// The same object again (the tree was re-read): keep it, the view stays as it is.
				m_selectionSet.Objects[0] = e.Node.Tag;
				return;
			}
			m_selectionSet.Set(e.Node == null ? new object[0] : new object[] { e.Node.Tag });
		}

		private static void CollectExpanded(TreeNodeCollection nodes, ArrayList expanded)
		{
			foreach (TreeNode node in nodes)
			{
				if (node.IsExpanded)
				{
					expanded.Add(node.FullPath);
					CollectExpanded(node.Nodes, expanded);
				}
			}
		}

		private void Restore(TreeNodeCollection nodes, ArrayList expanded)
		{
			foreach (TreeNode node in nodes)
			{
				if (expanded.Contains(node.FullPath))
				{
					Fill(node);
					node.Expand();
					Restore(node.Nodes, expanded);
				}
			}
		}

		private static TreeNode Find(TreeNodeCollection nodes, string path)
		{
			foreach (TreeNode node in nodes)
			{
				if (node.FullPath == path)
					return node;
				TreeNode found = Find(node.Nodes, path);
				if (found != null)
					return found;
			}
			return null;
		}
	}

	/// <summary>
	/// The explorer's main window: the navigation tree on the left, the view of the selected
	/// object's type on the right, the commands of the selection's type in the Actions menu (and
	/// on right-click), the status bar below.
	/// </summary>
	public class ExplorerForm : Form
	{
		private readonly NavigationControl m_navigation = new NavigationControl();
		private readonly ExplorerStatusBar m_statusBar = new ExplorerStatusBar();
		private readonly SplitContainer m_split = new SplitContainer();
		private readonly MenuStrip m_menu = new MenuStrip();
		private readonly ToolStripMenuItem m_actions = new ToolStripMenuItem("&Actions");
		private IExplorerControl m_view;
		private ExplorerSelectionSet m_viewSelection;

		/// <summary>Raised after the commands menu was rebuilt for a new selection.</summary>
		public event EventHandler CommandsUpdated;

		public ExplorerForm()
		{
			Size = new Size(1000, 680);
			StartPosition = FormStartPosition.CenterScreen;
			m_split.Dock = DockStyle.Fill;
			m_split.FixedPanel = FixedPanel.Panel1;
			m_navigation.Dock = DockStyle.Fill;
			m_split.Panel1.Controls.Add(m_navigation);
			ToolStripMenuItem file = new ToolStripMenuItem("&File");
			file.DropDownItems.Add("E&xit", null, delegate { Close(); });
			ToolStripMenuItem view = new ToolStripMenuItem("&View");
			view.DropDownItems.Add("&Refresh", null, delegate { RefreshContents(); });
			ToolStripMenuItem tools = new ToolStripMenuItem("&Tools");
			m_administration = (ToolStripMenuItem)tools.DropDownItems.Add("&Administration...", null, delegate { ShowAdministration(); });
			tools.DropDownOpening += delegate { m_administration.Enabled = AdministrationTabs.Count > 0; };
			m_menu.Items.AddRange(new ToolStripItem[] { file, m_actions, view, tools });
			Controls.Add(m_split);
			Controls.Add(m_statusBar);
			Controls.Add(m_menu);
			MainMenuStrip = m_menu;
			m_navigation.SelectionSet.Changed += OnNavigationChanged;
			m_navigation.Tree.NodeMouseClick += delegate(object sender, TreeNodeMouseClickEventArgs e)
			{
				if (e.Button == MouseButtons.Left && m_view != ViewOf(m_navigation.SelectionSet.GetSingleSelection()))
					OnNavigationChanged(sender, e);
			};
		}

		public NavigationControl NavigationControl
		{
			get { return m_navigation; }
		}

		/// <summary>The view showing the navigation's selected object.</summary>
		public IExplorerControl ViewControl
		{
			get { return m_view; }
		}

		public ExplorerStatusBar ExplorerStatusBar
		{
			get { return m_statusBar; }
		}

		public ToolStripMenuItem ActionsMenu
		{
			get { return m_actions; }
		}

		private readonly ToolStripMenuItem m_administration;

		/// <summary>The app plug-ins' administration pages (controls; their Text names the tab).</summary>
		public readonly ArrayList AdministrationTabs = new ArrayList();

		/// <summary>The administration dialog: one tab per page of the plug-ins.</summary>
		public void ShowAdministration()
		{
			using (ExplorerDialog dialog = new ExplorerDialog())
			{
				dialog.Text = "Administration";
				dialog.ClientSize = new Size(480, 360);
				TabControl tabs = new TabControl();
				tabs.Dock = DockStyle.Fill;
				foreach (Control page in AdministrationTabs)
				{
					TabPage tab = new TabPage(page.Text.Length > 0 ? page.Text : page.GetType().Name);
					page.Dock = DockStyle.Fill;
					tab.Controls.Add(page);
					tabs.TabPages.Add(tab);
				}
				Button close = new Button();
				close.Text = "Close";
				close.Dock = DockStyle.Bottom;
				close.DialogResult = DialogResult.Cancel;
				dialog.CancelButton = close;
				dialog.Controls.Add(tabs);
				dialog.Controls.Add(close);
				dialog.ShowDialog(this);
				// The pages outlive the dialog: the next one shows them again.
				foreach (TabPage tab in tabs.TabPages)
					tab.Controls.Clear();
			}
		}

		/// <summary>The selection the commands work on: the view's, else the navigation's.</summary>
		public ExplorerSelectionSet CurrentSelectionSet
		{
			get
			{
				ExplorerSelectionSet view = m_view == null ? null : m_view.SelectionSet;
				if (view != null && view.Objects.Count > 0)
					return view;
				return m_navigation.SelectionSet;
			}
		}

		/// <summary>Re-reads the navigation tree and the shown view.</summary>
		public void RefreshContents()
		{
			m_navigation.Refresh();
			if (m_view != null)
				m_view.Refresh();
		}

		private void OnNavigationChanged(object sender, EventArgs e)
		{
			IExplorerObject obj = m_navigation.SelectionSet.GetSingleSelection();
			ShowView(ViewOf(obj), obj);
		}

		private static IExplorerControl ViewOf(IExplorerObject obj)
		{
			IExplorerObjectType type = obj == null ? null : ExplorerApp.Application.ExplorerTypeManager[obj.GetType()];
			return type == null || type.ViewProvider == null ? null : type.ViewProvider.Control;
		}

		/// <summary>
		/// Shows an object's own view (its type's view provider) in place of the navigation's, as a
		/// double-click on it in a view asks; a click on the navigation's selection goes back.
		/// </summary>
		public void ShowObjectView(IExplorerObject obj)
		{
			IExplorerControl view = ViewOf(obj);
			if (view != null)
				ShowView(view, obj);
		}

		private void ShowView(IExplorerControl view, IExplorerObject obj)
		{
			if (m_view != null)
				m_view.Deactivate();
			if (view != m_view)
			{
				m_split.Panel2.Controls.Clear();
				if (m_viewSelection != null)
					m_viewSelection.Changed -= OnViewSelectionChanged;
				m_view = view;
				if (view != null)
				{
					view.Control.Dock = DockStyle.Fill;
					m_split.Panel2.Controls.Add(view.Control);
				}
			}
			if (m_view != null && obj != null)
			{
				try
				{
					m_view.Activate(obj);
				}
				catch (Exception ex)
				{
					Connectivity.Common.CommonMessageBox.Show(ex);
				}
			}
			HookViewSelection();
			UpdateCommands();
		}

		/// <summary>Follows the selection of the view (a MultiViewControl's active view changes with it).</summary>
		private void HookViewSelection()
		{
			if (m_viewSelection != null)
				m_viewSelection.Changed -= OnViewSelectionChanged;
			m_viewSelection = m_view == null ? null : m_view.SelectionSet;
			if (m_viewSelection != null)
				m_viewSelection.Changed += OnViewSelectionChanged;
			MultiViewControl multi = m_view as MultiViewControl;
			if (multi != null)
			{
				multi.ActiveViewChanged -= OnActiveViewChanged;
				multi.ActiveViewChanged += OnActiveViewChanged;
			}
		}

		private void OnActiveViewChanged(object sender, EventArgs e)
		{
			HookViewSelection();
			UpdateCommands();
		}

		private void OnViewSelectionChanged(object sender, EventArgs e)
		{
			UpdateCommands();
		}

		/// <summary>Rebuilds the Actions menu for the current selection (each command's OnUpdate runs).</summary>
		public void UpdateCommands()
		{
			m_actions.DropDownItems.Clear();
			ExplorerSelectionSet selection = CurrentSelectionSet;
			foreach (ToolStripItem item in BuildItems(selection))
				m_actions.DropDownItems.Add(item);
			m_actions.Enabled = m_actions.DropDownItems.Count > 0;
			EventHandler handler = CommandsUpdated;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		public ContextMenuStrip BuildContextMenu(ExplorerSelectionSet selection)
		{
			ArrayList items = BuildItems(selection);
			if (items.Count == 0)
				return null;
			ContextMenuStrip menu = new ContextMenuStrip();
			foreach (ToolStripItem item in items)
				menu.Items.Add(item);
			return menu;
		}

		/// <summary>The command menu of the selection's object type.</summary>
		public static CommandMenu GetCommandMenu(ExplorerSelectionSet selection)
		{
			if (selection == null || selection.Objects.Count == 0)
				return null;
			IExplorerObjectType type = ExplorerApp.Application.ExplorerTypeManager[selection.Objects[0].GetType()];
			if (type == null)
				return null;
			CommandMenu menu = type.CommandMenu;
			if (menu == null && type.CommandProvider != null)
				menu = type.CommandProvider.GetCommandMenu(selection);
			return menu;
		}

		private ArrayList BuildItems(ExplorerSelectionSet selection)
		{
			ArrayList items = new ArrayList();
			CommandMenu menu = GetCommandMenu(selection);
			if (menu == null)
				return items;
			ExplorerCommandContext context = new ExplorerCommandContext(selection, m_navigation.SelectionSet);
			foreach (CommandMenu.Item entry in menu.Items)
			{
				if (entry.IsSeparator)
				{
					items.Add(new ToolStripSeparator());
					continue;
				}
				ExplorerCommand.CommandState state = new ExplorerCommand.CommandState();
				try
				{
					entry.Command.OnUpdate(context, ref state);
				}
				catch (Exception)
				{
					state.Enabled = false;
				}
				ToolStripMenuItem item = new ToolStripMenuItem(entry.Caption);
				item.Enabled = state.Enabled;
				item.Visible = state.Visible;
				item.Checked = state.Checked;
				item.Tag = entry.Command;
				ExplorerCommand command = entry.Command;
				item.Click += delegate { Run(command, selection); };
				if (state.Visible)
					items.Add(item);
			}
			return items;
		}

		/// <summary>Runs a command on selection and reports what it changed.</summary>
		public void Run(ExplorerCommand command, ExplorerSelectionSet selection)
		{
			ExplorerCommandContext context = new ExplorerCommandContext(selection, m_navigation.SelectionSet);
			try
			{
				command.OnExecute(context);
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show(ex);
			}
			context.ChangeList.Publish();
			UpdateCommands();
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			m_split.SplitterDistance = Math.Min(260, Math.Max(50, m_split.Width / 3));
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			if (m_view != null)
				m_view.Deactivate();
			// The views belong to their object types (shared), not to this window: they outlive it.
			m_split.Panel2.Controls.Clear();
			base.OnFormClosed(e);
		}
	}
}
